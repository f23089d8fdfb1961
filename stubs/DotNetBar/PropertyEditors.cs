// Stand-in for DevComponents DotNetBar (no registry serves it): the value editors a property class names
// in its attributes (an in-place editor control, and the slider and integer bounds).
using System;
using System.ComponentModel;
using System.Drawing;

namespace DevComponents.DotNetBar
{
    public interface IPropertyValueEditor
    {
        Font EditorFont { get; set; }
        bool IsEditorFocused { get; }
        void FocusEditor();
        object EditValue { get; set; }
        event EventHandler EditValueChanged;
    }

    [AttributeUsage(AttributeTargets.Property)]
    public abstract class PropertyValueEditor : Attribute
    {
        public abstract IPropertyValueEditor CreateEditor(PropertyDescriptor propertyDescriptor, object targetObject);
    }

    [AttributeUsage(AttributeTargets.Property)]
    public class PropertySliderEditor : Attribute
    {
        public PropertySliderEditor(int minimumValue, int maximumValue) { MinimumValue = minimumValue; MaximumValue = maximumValue; }
        public int MinimumValue { get; }
        public int MaximumValue { get; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyIntegerEditor : Attribute
    {
        public PropertyIntegerEditor(int minimumValue, int maximumValue) { MinimumValue = minimumValue; MaximumValue = maximumValue; }
        public int MinimumValue { get; }
        public int MaximumValue { get; }
    }
}
