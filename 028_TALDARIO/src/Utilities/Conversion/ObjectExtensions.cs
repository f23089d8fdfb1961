/*
 * Extends every object with a conversion to a requested type.
 */
using System;

namespace Utilities.Conversion
{
    static class ObjectExtensions
    {
        public static long StoredValue = 0;
        /// <summary>
        /// Convert.ChangeType throws when no conversion to T exists.
        /// </summary>
        internal static T ConvertTo<T>(this object o) { return (T)Convert.ChangeType(o, typeof(T)); }
    }
}
