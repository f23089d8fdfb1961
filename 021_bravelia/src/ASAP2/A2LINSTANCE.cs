/*
 * Holds an instance node that points at a typedef by name, together with its address and optional
 * layout, dimension, refresh, link and access settings, all read from one parameter list.
 * RefTypedef resolves the name through the owning project's TypeDefDict on first use and caches
 * the result. Setting TypedefName clears that cache. getRefNodes searches every module's children
 * for instanced nodes whose RefInstance is this object. The description falls back to the
 * typedef's description when the node's own is empty.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Comm;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace bravelia.ASAP2
{
    public sealed class A2LINSTANCE : A2LADDRESS
    {
        private string typedefName;
        private A2LTYPEDEF refTypedef;
        private INDEX_MODE layout;
        private bool readWrite;
        private int[] matrixDim;

        internal A2LINSTANCE(int startLine)
          : base(startLine)
        {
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
                // Dropping the cached typedef makes the next RefTypedef read look up the new name.
                this.refTypedef = (A2LTYPEDEF)null;
            }
        }

        [DefaultValue(INDEX_MODE.NotSet)]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public INDEX_MODE Layout
        {
            get => this.layout;
            set => this.layout = value;
        }


        [DefaultValue(false)]
        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public bool ReadWrite
        {
            get => this.readWrite;
            set => this.readWrite = value;
        }

        [Category("Data")]
        public int[] MatrixDim
        {
            get => this.matrixDim;
            set => this.matrixDim = value;
        }

        [System.Xml.Serialization.XmlIgnore]
        [Category("Data")]
        [ReadOnly(true)]
        public A2LTYPEDEF RefTypedef
        {
            get
            {
                // A failed lookup leaves the field null, so the dictionary is queried again on
                // every later read until the name resolves.
                if (this.refTypedef == null)
                    this.getParent<A2LPROJECT>().TypeDefDict.TryGetValue(this.typedefName, out this.refTypedef);
                return this.refTypedef;
            }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The base class parses its shared fields first. This method then resumes two entries
            // past startIndex, where the typedef name and address come next.
            base.parseInternal(parser, ref parameterList, startIndex);
            int index = startIndex + 2;
            // This assigns the field directly, bypassing the setter, so the typedef cache is not
            // cleared here.
            this.typedefName = parameterList[index++];
            this.Address = (uint)parameterList[index++].parse2IntVal();
            // Each keyword consumes exactly as many following values as it takes. Any unrecognized
            // token is skipped one entry at a time.
            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case "LAYOUT":
                        this.Layout = this.parse2Enum<INDEX_MODE>(parameterList[index++], parser, false);
                        continue;
                    case "ECU_ADDRESS_EXTENSION":
                        this.AddressExtension = (int)parameterList[index++].parse2IntVal();
                        continue;
                    case "DISPLAY_IDENTIFIER":
                        this.mDisplayName = parameterList[index++];
                        continue;
                    case "MATRIX_DIM":
                        // parseIntArray advances index by reference past all dimension values it
                        // reads.
                        this.MatrixDim = A2LParser.parseIntArray(ref index, ref parameterList);
                        continue;
                    case "MAX_REFRESH":
                        // MAX_REFRESH takes two values, in order: the unit, then the rate.
                        this.MaxRefreshUnit = (ScalingUnits)(int)parameterList[index++].parse2IntVal();
                        this.MaxRefreshRate = (int)parameterList[index++].parse2IntVal();
                        continue;
                    case "READ_WRITE":
                        // READ_WRITE is a bare flag and consumes no value.
                        this.ReadWrite = true;
                        continue;
                    case "SYMBOL_LINK":
                        this.SymbolLink = parameterList[index++];
                        this.SymbolOffset = (int)parameterList[index++].parse2IntVal();
                        continue;
                    case "MODEL_LINK":
                        this.ModelLink = parameterList[index++];
                        continue;
                    case "CALIBRATION_ACCESS":
                        this.CalibAccess = this.parse2Enum<CALIBRATION_ACCESS>(parameterList[index++], parser, false);
                        continue;
                    default:
                        continue;
                }
            }
            return true;
        }

        public override int getMemorySize() => 0;

        /// <summary>
        /// Returns the node's own description, or the typedef's description when the node's is null
        /// or empty and the typedef resolves.
        /// </summary>
        private string getDescription()
        {
            string description = this.Description;
            if (string.IsNullOrEmpty(description) && this.RefTypedef != null)
                return this.RefTypedef.Description;
            return description;
        }

        public sealed override A2LNODE[] getRefNodes()
        {
            List<A2LNODE> a2LnodeList = new List<A2LNODE>();
            foreach (A2LMODULE nodeList in this.getParent<A2LPROJECT>().getNodeList<A2LMODULE>(false))
            {
                foreach (A2LNODE child in nodeList.Childs)
                {
                    // IsInstanced is tested before the cast to A2LADDRESS, so only instanced
                    // children are cast and compared by reference to this object.
                    if (child.IsInstanced && (object)((A2LADDRESS)child).RefInstance == this)
                        a2LnodeList.Add(child);
                }
            }
            return a2LnodeList.ToArray();
        }

        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) => this.getDescriptionAndAnnotation(this.getDescription(), addUserObjects, maxLines);
    }

}
