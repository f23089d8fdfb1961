/*
 * Plain data holders describe a property panel: groups hold items keyed by integer, and each item
 * carries its kind, value, limits, tooltip, error flag and colours. Both classes keep a logical
 * visibility, given at construction, apart from a UI visibility that always starts true, and both
 * carry an index field for a runtime control. No behaviour lives here beyond storing and returning
 * values.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ValnoTix
{

  public static class Types
  {

    /// <summary>
    /// The propertyGroup class inside contains a list of properties (propertyItems). It offers the possibility
    /// to temporary hide the group (the logicallyIsVisible property)
    /// </summary>
    public class propertyGroup
    {
      private bool logicallyIsVisible;
      private bool UiIsVisible;
      private bool groupIsEnabled;
      private string groupDescription;
      private Dictionary<int, propertyItem> itemDictionary;
      /// <summary>
      /// Not set by the constructor, so it starts at 0, while propertyItem starts its index at -1.
      /// </summary>
      private int runtimePropertyControlAssignedIndex;

      /// <summary>
      /// The dictionary is stored by reference, not copied, so later changes the caller makes to it
      /// show through ItemDictionary.
      /// </summary>
      public propertyGroup(string description, Dictionary<int, propertyItem> itemDictionary, bool logicallyvisible = true, bool enabled = true)
      {
        this.itemDictionary = itemDictionary;
        groupDescription = description;
        logicallyIsVisible = logicallyvisible;
        groupIsEnabled = enabled;
        // UI visibility starts true whatever logicallyvisible says.
        UiIsVisible = true;
      }

      public Dictionary<int, propertyItem> ItemDictionary
      {
        get { return itemDictionary; }
        set { itemDictionary = value; }
      }
      public string Description
      {
        get { return groupDescription; }
        set { groupDescription = value; }
      }

      public int PropertyControlAssignedIndex
      {
        get { return runtimePropertyControlAssignedIndex; }
        set { runtimePropertyControlAssignedIndex = value; }
      }

      public bool Logicallyisible
      {
        get { return logicallyIsVisible; }
        set { logicallyIsVisible = value; }
      }

      public bool Uivisible
      {
        get { return UiIsVisible; }
        set { UiIsVisible = value; }
      }

      public bool Enabled
      {
        get { return groupIsEnabled; }
        set { groupIsEnabled = value; }
      }
    }

    public class propertyItem
    {
      string name;
      string description;
      PROPERTYCONTROL_ITEMTYPE PropertyControlItemType;
      Control customControl;
      /// <summary>
      /// value and values are untyped; what they hold depends on the item type.
      /// </summary>
      object value;
      object values;
      private bool Uienabled;
      private bool logicallyVisible;
      private bool UiVisible;
      private Color foregroundColor;
      private Color backgroundColor;
      private int customHeight;
      private int myPropertyControlAssignedIndex; 
      private double myMinimum;
      private double myMaximum;
      private string myTooltip;
      private bool myIsInError;

      /// <summary>
      /// Defaults: default(Color) is Color.Empty, customHeight is -1, and the limits are NaN. Any
      /// comparison with NaN is false, so code reading Minimum or Maximum must test double.IsNaN
      /// before using them in a range check.
      /// </summary>
      public propertyItem(string name, string description, PROPERTYCONTROL_ITEMTYPE pcit = PROPERTYCONTROL_ITEMTYPE.TEXT, Control customControl = null, object value = null, object values = null,
        bool enabled = true, bool visible = true, Color foregroundColor = default(Color), Color backgroundColor = default(Color), int customHeight = -1, double minimum = Double.NaN,
        double maximum = Double.NaN, string tooltip = "", bool isInError = false)
      {
        this.name = name;
        this.description = description;
        this.PropertyControlItemType = pcit;
        this.customControl = customControl;
        this.value = value;
        this.values = values;
        this.Uienabled = enabled;
        // The visible argument sets only the logical visibility; UiVisible is set to true
        // separately below.
        this.logicallyVisible = visible;
        this.foregroundColor = foregroundColor;
        this.backgroundColor = backgroundColor;
        this.customHeight = customHeight;
        this.myMinimum = minimum;
        this.myMaximum = maximum;
        this.myTooltip = tooltip;
        this.myIsInError = isInError;
        this.UiVisible = true;
        // Starts at -1 rather than 0, unlike the group's index.
        this.myPropertyControlAssignedIndex = -1;
      }
      public string Name { get { return name; } }
      public bool Enabled
      {
        get { return Uienabled; }
        set { Uienabled = value; }
      }
      public bool Logicallyvisible
      {
        get { return logicallyVisible; }
        set { logicallyVisible = value; }
      }
      public bool Uivisible
      {
        get { return UiVisible; }
        set { UiVisible = value; }
      }
      public Color Backgroundcolor
      {
        get { return backgroundColor; }
        set { backgroundColor = value; }
      }
      public Color Foregroundcolor
      {
        get { return foregroundColor; }
        set { foregroundColor = value; }
      }

      public int CustomHeight
      {
        get { return customHeight; }
        set { customHeight = value; }
      }
      /// <summary>
      /// These accessors are internal, so only code in this assembly can read or change the
      /// description, custom control and values.
      /// </summary>
      internal int GetAssignedIndex() { return myPropertyControlAssignedIndex; }
      internal void SetAssignedIndex(int index) { myPropertyControlAssignedIndex = index; }
      public PROPERTYCONTROL_ITEMTYPE PropertyItemType { get => PropertyControlItemType; set => PropertyControlItemType = value; }
      internal string GetDescription() { return description; }
      internal void SetDescription(string newDescription) { description = newDescription; }
      internal Control GetCustomControl() { return customControl; }
      internal void SetCustomControl(Control control) { customControl = control; }
      internal object GetValue() { return value; }
      internal void SetValue(object newValue) { value = newValue; }
      internal object GetValues() { return values; }
      internal void SetValues(object newValues) { values = newValues; }
      public double Minimum { get => myMinimum; set => myMinimum = value; }
      public double Maximum { get => myMaximum; set => myMaximum = value; }
      public string Tooltip { get => myTooltip; set => myTooltip = value; }
      public bool IsInError { get => myIsInError; set => myIsInError = value; }
    }

    /// <summary>
    /// The values are explicit and skip 3, 8 and 9, so code must not treat them as a dense range or
    /// use them directly as array indexes.
    /// </summary>
    public enum PROPERTYCONTROL_ITEMTYPE
    {
      GROUPTITLE = 0,
      LABEL = 1,
      TEXT = 2,
      TRUEFALSECHECKBOX = 4,
      THREESTATECHECKBOX = 5,
      COMBOBOX = 6,
      COMMAND = 7,
      CUSTOM = 10
    }
  }
}
