/*
 * Represents a transformer node parsed from exactly seven positional values: name, version, 32-bit
 * and 64-bit executables, timeout, trigger and inverse transformer name, with no optional
 * keywords. The inverse name is resolved lazily through the owning project's TransformerDict and
 * cached until InverseTransformer is set again. An empty name or NO_INVERSE_TRANSFORMER resolves
 * to null without a lookup. getRefNodes returns the resolved inverse transformer when there is
 * one, and an empty array otherwise.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Comm;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ExpandableObjectConverter lets a property grid expand this node to show its properties.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class A2LTRANSFORMER : A2LNAMEDNODE
    {
        private string inverseTransformer;
        private A2LTRANSFORMER refInverseTransformer;
        private string version;
        private string executable32;
        private string executable64;
        private uint timeout;
        private TriggerType trigger;

        internal A2LTRANSFORMER(int startLine)
          : base(startLine)
        {
        }

        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public string Version
        {
            get => this.version;
            set => this.version = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string Executable32
        {
            get => this.executable32;
            set => this.executable32 = value;
        }

        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public string Executable64
        {
            get => this.executable64;
            set => this.executable64 = value;
        }

        [DefaultValue(typeof(uint), "0")]
        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public uint Timeout
        {
            get => this.timeout;
            set => this.timeout = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public TriggerType Trigger
        {
            get => this.trigger;
            set => this.trigger = value;
        }

        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        [TypeConverter(typeof(TCTransformerRef))]
        public string InverseTransformer
        {
            get => this.inverseTransformer;
            set
            {
                this.inverseTransformer = value;
                // Resetting the cached reference makes RefInverseTransormer resolve the new name
                // on its next read.
                this.refInverseTransformer = (A2LTRANSFORMER)null;
            }
        }

        [ReadOnly(true)]
        [System.Xml.Serialization.XmlIgnore]
        [Category("Data")]
        public A2LTRANSFORMER RefInverseTransormer
        {
            get
            {
                // The sentinel name and an empty name both mean there is no inverse, so no
                // dictionary lookup is made for them.
                if (string.IsNullOrEmpty(this.InverseTransformer) || this.InverseTransformer == "NO_INVERSE_TRANSFORMER")
                    return (A2LTRANSFORMER)null;
                if (this.refInverseTransformer == null)
                    this.getParent<A2LPROJECT>().TransformerDict.TryGetValue(this.InverseTransformer, out this.refInverseTransformer);
                return this.refInverseTransformer;
            }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.Name = parameterList[index++];
            this.Version = parameterList[index++];
            this.Executable32 = parameterList[index++];
            this.Executable64 = parameterList[index++];
            this.Timeout = (uint)parameterList[index++].parse2IntVal();
            this.Trigger = this.parse2Enum<TriggerType>(parameterList[index++], parser, false);
            // Assigning through the setter here also clears any cached inverse reference.
            this.InverseTransformer = parameterList[index++];
            return true;
        }

        public override A2LNODE[] getRefNodes()
        {
            List<A2LNODE> a2LnodeList = new List<A2LNODE>();
            // The array holds at most one element, the resolved inverse transformer.
            if (this.RefInverseTransormer != null)
                a2LnodeList.Add((A2LNODE)this.RefInverseTransormer);
            return a2LnodeList.ToArray();
        }
    }

}
