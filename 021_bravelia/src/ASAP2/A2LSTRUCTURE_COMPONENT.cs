/*
 * Describes one component of a structure: its name, the typedef it uses, its address offset within
 * the structure, and optional layout, matrix dimensions and symbol type link. The first three
 * values are read by position and the rest by keyword. RefTypedef lazily resolves the typedef name
 * through the owning project's TypeDefDict and caches the result until TypedefName is set again.
 * An offset of uint.MaxValue means no offset has been set.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    public sealed class A2LSTRUCTURE_COMPONENT : A2LNAMEDNODE
    {
        private string typedefName;
        private A2LTYPEDEF refTypedef;
        private uint addressOffset;
        private INDEX_MODE layout;
        private int[] matrixDim;
        private string symbolTypeLink;

        internal A2LSTRUCTURE_COMPONENT(int startLine)
          : base(startLine)
        {
            // uint.MaxValue marks an unset offset. It matches the DefaultValue below, so
            // XmlSerializer omits the attribute while the offset is unset.
            this.addressOffset = uint.MaxValue;
        }

        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public uint AddressOffset
        {
            get => this.addressOffset;
            set => this.addressOffset = value;
        }

        [TypeConverter(typeof(TCTypedefRef))]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string TypedefName
        {
            get => this.typedefName;
            set
            {
                this.typedefName = value;
                // Clearing the cache forces RefTypedef to look up the new name on its next read.
                this.refTypedef = (A2LTYPEDEF)null;
            }
        }

        [Category("Data")]
        [DefaultValue(INDEX_MODE.NotSet)]
        [System.Xml.Serialization.XmlAttribute]
        public INDEX_MODE Layout
        {
            get => this.layout;
            set => this.layout = value;
        }

        [Category("Data")]
        public int[] MatrixDim
        {
            get => this.matrixDim;
            set => this.matrixDim = value;
        }

        [ReadOnly(true)]
        [System.Xml.Serialization.XmlIgnore]
        [Category("Data")]
        public A2LTYPEDEF RefTypedef
        {
            get
            {
                // A name that is not found leaves the cache null, so the lookup is retried on each
                // read.
                if (this.refTypedef == null)
                    this.getParent<A2LPROJECT>().TypeDefDict.TryGetValue(this.typedefName, out this.refTypedef);
                return this.refTypedef;
            }
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data.Link")]
        public string SymbolTypeLink
        {
            get => this.symbolTypeLink;
            set => this.symbolTypeLink = value;
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.Name = parameterList[index++];
            // This writes the field directly rather than through the setter, so the cached typedef
            // is not reset during parsing.
            this.typedefName = parameterList[index++];
            this.AddressOffset = (uint)parameterList[index++].parse2IntVal();
            while (index < parameterList.Count)
            {
                // Only LAYOUT, MATRIX_DIM and SYMBOL_TYPE_LINK are recognized. Any other token is
                // skipped without consuming a value.
                switch (parameterList[index++])
                {
                    case "LAYOUT":
                        this.Layout = this.parse2Enum<INDEX_MODE>(parameterList[index++], parser, false);
                        continue;
                    case "MATRIX_DIM":
                        this.MatrixDim = A2LParser.parseIntArray(ref index, ref parameterList);
                        continue;
                    case "SYMBOL_TYPE_LINK":
                        this.SymbolTypeLink = parameterList[index++];
                        continue;
                    default:
                        continue;
                }
            }
            return true;
        }
    }

}
