/*
 * Contract for a row control that takes a name, look, tooltip and value from its host, and reports
 * user actions through an event whose details are then fetched.
 */
using System;
using System.Windows.Forms;
namespace EditSelectContracts
{
    internal interface IEditSelectControl
    {
        void SetSourceObjectName(string sourceObjectName);
        void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError);
        void SetTooltip(string tooltip);
        void SetValue(object value);
        event EventHandler SomethingHasHappened;
        void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue);
    }
}
