/*
 * Defines the collection and enum types for the ASAP2 model. A list of A2LNODE items can return
 * the items of one subtype. Three string-keyed sorted dictionaries hold computation methods,
 * record layouts and value tables, and a ulong-keyed dictionary holds AdaptiveState entries. Each
 * dictionary has a Clone that copies entries into a new instance of its own type, and two enums
 * describe XCP header length and stop bits.
 */
using bravelia.ASAP2.Helpers;
using System;
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    #region A2LNodeList
    [System.Xml.Serialization.XmlType(AnonymousType = true)]
    public sealed class A2LNodeList : System.Collections.Generic.List<A2LNODE>
    {
        /// <summary>
        /// Returns a new List&lt;T&gt;, not an array, keeping the list's order. The `is` test
        /// matches subtypes of T as well and skips null items, so no match gives an empty list.
        /// </summary>
        public System.Collections.Generic.List<T> ToArray<T>() where T : A2LNODE
        {
            System.Collections.Generic.List<T> arr = new System.Collections.Generic.List<T>();
            foreach (A2LNODE item in this)
            {
                if (item is T)
                {
                    arr.Add((T)(object)item);
                }
            }
            return arr;
        }
    }
    #endregion
    public sealed class A2LCompDict : System.Collections.Generic.SortedDictionary<string, A2LCOMPU_METHOD>, System.ICloneable
    {
        /// <summary>
        /// Assigns each key-value pair into a new dictionary, which keeps the same key order. The
        /// values are not cloned here: both dictionaries end up holding what plain assignment gives
        /// for A2LCOMPU_METHOD.
        /// </summary>
        public object Clone()
        {
            A2LCompDict compDict = new A2LCompDict();
            System.Collections.Generic.SortedDictionary<string, A2LCOMPU_METHOD>.Enumerator dictEnum = this.GetEnumerator();
            while (dictEnum.MoveNext())
            {
                compDict[dictEnum.Current.Key] = dictEnum.Current.Value;
            }
            return compDict;
        }
    }

    public sealed class A2LRecLayDict : System.Collections.Generic.SortedDictionary<string, A2LRECORD_LAYOUT>, System.ICloneable
    {
        /// <summary>
        /// Copies entries the same way as the computation-method dictionary, without calling Clone
        /// on any value.
        /// </summary>
        public object Clone()
        {
            A2LRecLayDict compDict = new A2LRecLayDict();
            System.Collections.Generic.SortedDictionary<string, A2LRECORD_LAYOUT>.Enumerator dictEnum = this.GetEnumerator();
            while (dictEnum.MoveNext())
            {
                compDict[dictEnum.Current.Key] = dictEnum.Current.Value;
            }
            return compDict;
        }
    }

    public sealed class A2LCompVTabDict : System.Collections.Generic.SortedDictionary<string, A2LCOMPU_VTAB>, System.ICloneable
    {
        public object Clone()
        {
            A2LCompVTabDict compDict = new A2LCompVTabDict();
            System.Collections.Generic.SortedDictionary<string, A2LCOMPU_VTAB>.Enumerator dictEnum = this.GetEnumerator();
            while (dictEnum.MoveNext())
            {
                compDict[dictEnum.Current.Key] = dictEnum.Current.Value;
            }
            return compDict;
        }
    }
}

namespace bravelia.ASAP2.Helpers
{
    public sealed class AdaptiveCharDict : System.Collections.Generic.Dictionary<ulong, AdaptiveState>, System.ICloneable
    {
        /// <summary>
        /// Unlike the sorted dictionaries, this is a hash Dictionary, so enumeration order is not
        /// defined by key.
        /// </summary>
        public object Clone()
        {
            AdaptiveCharDict compDict = new AdaptiveCharDict();
            System.Collections.Generic.Dictionary<ulong, AdaptiveState>.Enumerator dictEnum = this.GetEnumerator();
            while (dictEnum.MoveNext())
            {
                compDict[dictEnum.Current.Key] = dictEnum.Current.Value;
            }
            return compDict;
        }
    }
}

namespace bravelia.ASAP2.XCP
{
    #region XcpTransportLayerType
    /// <summary>
    /// Zero is the explicit not-set value, so a default-initialised field reads as NotSet.
    /// </summary>
    public enum HeaderLenType
    {
        /// <summary>
        /// Value not set
        /// </summary>
        NotSet = 0,
        /// <summary>
        /// 1 byte
        /// </summary>
        BYTE = 1,
        CTR_BYTE = 2,
        FILL_BYTE = 3,
        /// <summary>
        /// 2 bytes
        /// </summary>
        WORD = 4,
        CTR_WORD = 5,
        FILL_WORD = 6,
    }

    /// <summary>
    /// Each member's number equals its count of stop bits. No member is zero, so default(StopBits)
    /// matches no named value.
    /// </summary>
    public enum StopBits
    {
        ONE_STOP_BIT = 1,
        TWO_STOP_BITS = 2
    }
    #endregion
}
