/*
 * Limits a property grid drop-down to the measurement names of the enclosing project, plus a null
 * entry for clearing the value. The list is exclusive, so typed text is not accepted.
 */
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.ASAP2;

namespace bravelia.ASAP2.Helpers {
    public sealed class TCMeasurementRef : TypeConverter {
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) {
            return true;
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) {
            return true;
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            List<string> list = new List<string>(((A2LNODE)context.Instance).getParent<A2LPROJECT>().MeasDict.Keys)
            {
                null
            };
            // The null entry sorts first, because the default string comparer orders null before
            // any string.
            list.Sort();
            return new StandardValuesCollection(list.ToArray());
        }
    }
}
