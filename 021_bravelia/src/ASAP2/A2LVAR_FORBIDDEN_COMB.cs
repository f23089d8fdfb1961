/*
 * Stores forbidden variant combinations as criterion-to-value pairs read from consecutive token
 * pairs. A proxy property exposes the same dictionary in a form the XML serializer can handle.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LVAR_FORBIDDEN_COMB : A2LNODE
    {
        internal A2LVAR_FORBIDDEN_COMB(int startLine) : base(startLine) { this.m_forbiddenCombDict = new Dictionary<string, string>(); }

        /// <summary>
        /// The dictionary is created once in the constructor and never replaced; the proxy setter
        /// writes into this same instance.
        /// </summary>
        readonly Dictionary<string, string> m_forbiddenCombDict;
        [Category("Data"), XmlIgnore]
        public Dictionary<string, string> ForbiddenDict { get { return this.m_forbiddenCombDict; } }

        /// <summary>
        /// ForbiddenDict carries XmlIgnore, so this read-write proxy is the member XML
        /// serialization sees. Each get wraps the live dictionary in a new proxy, and set hands the
        /// dictionary to value.getDict.
        /// </summary>
        [Browsable(false)]
        public bravelia.ASAP2.Helpers.DictionaryProxy<string, string> ForbiddenDict_
        {
            get { return new DictionaryProxy<string, string>(this.ForbiddenDict); }
            set { value.getDict(this.ForbiddenDict); }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // C# evaluates the indexer argument before the right-hand side, so the first token of
            // each pair is the key and the second is the value. A repeated key overwrites the
            // earlier value rather than throwing.
            while (i < parameterList.Count)
                ForbiddenDict[parameterList[i++]] = parameterList[i++];
            return true;
        }
    }
}
