/*
 * Builds a property grid drop-down of unit texts gathered from the project's units and from the
 * conversion references of the enclosing module. Typed text is still accepted, because the list is
 * not exclusive. ConvertFrom turns an empty entry back into null.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using bravelia.ASAP2;

namespace bravelia.ASAP2.Helpers {
    public sealed class TCUnitRef : TypeConverter {
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) {
            return false;
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) {
            return true;
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            // The empty-string key is seeded first so that the list offers a blank choice. Sorting
            // places it ahead of every non-empty unit.
            Dictionary<string, string> uniqueUnits = new Dictionary<string, string>() { { string.Empty, null }};
            A2LNODE node = ((A2LNODE)context.Instance);
            foreach (KeyValuePair<string, A2LUNIT> item in node.getParent<A2LPROJECT>().UnitDict) {
                string unit = item.Value.Display;
                if (!string.IsNullOrEmpty(unit)) uniqueUnits[unit] = null; // use Dictionary for unique values
            }
            foreach (A2LCONVERSION_REF convRef in node.getParent<A2LMODULE>().enumChildNodes<A2LCONVERSION_REF>()) {
                string unit = convRef.Unit;
                if (!string.IsNullOrEmpty(unit)) {
                    uniqueUnits[unit] = null; // use Dictionary for unique values
                    // Axis descriptions are only examined for characteristics whose own unit is
                    // non-empty. An axis unit under a characteristic that has no unit is therefore
                    // not listed.
                    if (convRef is A2LCHARACTERISTIC characteristic) {
                        foreach (A2LAXIS_DESCR axisDescr in characteristic.enumChildNodes<A2LAXIS_DESCR>())
                            if (!string.IsNullOrEmpty(axisDescr.Unit)) uniqueUnits[axisDescr.Unit] = null;
                    }
                }
            }
            List<string> units = new List<string>(uniqueUnits.Keys);
            units.Sort();
            return new StandardValuesCollection(units);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, System.Type sourceType) {
            if (sourceType == typeof(string))
                return true;
            return base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) {
            if (value is string str) {
                // An empty or cleared entry maps to null, so no blank unit string is stored. Input
                // that is not a string also yields null instead of going to the base converter.
                if (string.IsNullOrEmpty(str)) return null;
                return str;
            }
            return null;
        }
    }
}
