/*
 * Resolves the names listed in ASAP2 reference sections into node objects. On the first read of
 * ReferencedNodes, A2LREFERENCE looks up each parsed name in the project dictionary chosen by its
 * Type and caches the result. A2LREFBASE builds its own cache from all its A2LREFERENCE children
 * plus the groups named by its SUB_GROUP children. Setting References, or deleting a node, clears
 * the reference cache and calls resetReferences on the parent A2LREFBASE, so both caches are
 * rebuilt on the next read.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public abstract class A2LREFBASE : A2LNAMEDNODE, IA2LDescription
    {
        /// <summary>
        /// Null means the list must be rebuilt on the next read of ReferencedNodes.
        /// </summary>
        protected List<A2LNAMEDNODE> mReferencedNodes;

        protected A2LREFBASE(int startLine) : base(startLine)
        { }

        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor)), Category("Data"), XmlAttribute]
        public string Description { get; set; }

        [XmlIgnore, System.ComponentModel.Description("The list of refenced nodes within the ASAP2 hierarchy."), Category("Data")]
        public virtual List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                if (mReferencedNodes == null)
                {
                    mReferencedNodes = new List<A2LNAMEDNODE>();
                    var refs = getNodeList<A2LREFERENCE>(false);
                    // Children are visited last to first. Each child's own list is reversed
                    // relative to its names, so walking it backwards restores source order within
                    // that child.
                    for (int i = refs.Count - 1; i >= 0; i--)
                    {
                        var mref = refs[i];
                        for (int j = mref.ReferencedNodes.Count - 1; j >= 0; j--)
                        {
                            var refNode = mref.ReferencedNodes[j];
                            if (refNode == null)
                                throw new System.ArgumentException($"referencing the not named node {mref.ReferencedNodes[i]}");
                            mReferencedNodes.Add(refNode);
                        }
                    }
                    // Each group named by a SUB_GROUP child adds its own resolved references. The
                    // foreach cast throws InvalidCastException if an entry is not an A2LGROUP.
                    var subGrps = getNodeList<A2LSUB_GROUP>(false);
                    for (int i = 0; i < subGrps.Count; i++)
                        foreach (A2LGROUP grp in subGrps[i].ReferencedNodes)
                            mReferencedNodes.AddRange(grp.ReferencedNodes);
                }
                return mReferencedNodes;
            }
        }

        /// <summary>
        /// Clears the cache so the next read of ReferencedNodes rebuilds it.
        /// </summary>
        public void resetReferences() => mReferencedNodes = null;

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            string desc = getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
            // For example, a description "Engine" with 3 nodes gives "Engine\n\n3 references
            // contained."; an empty description gives "\n3 references contained.".
            return $"{desc}{(desc.Length > 0 ? "\n\n" : "\n")}{this.ReferencedNodes.Count} references contained.";
        }
    }

    public abstract class A2LREFERENCE : A2LNODE, IA2LDescription
    {
        /// <summary>
        /// Cache of resolved nodes; null forces the next read of ReferencedNodes to resolve again.
        /// </summary>
        List<A2LNAMEDNODE> mReferencedNodes;
        /// <summary>
        /// The raw names as parsed, in source order.
        /// </summary>
        List<string> mReferences;

        internal A2LREFERENCE(int startLine) : base(startLine)
        { }

        [Category("Data"), DefaultValue(null)]
        public List<string> References
        {
            get => mReferences;
            // Both this node's cache and the parent's aggregated cache are dropped, so neither
            // goes stale.
            set
            {
                mReferences = value;
                mReferencedNodes = null;
                getParent<A2LREFBASE>()?.resetReferences();
            }
        }

        [Description("The list of refenced nodes within the ASAP2 hierarchy."), XmlIgnore, Category("Data")]
        public List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                if (mReferencedNodes == null)
                {
                    mReferencedNodes = new List<A2LNAMEDNODE>();
                    if (this.References != null)
                    {
                        A2LPROJECT project = getParent<A2LPROJECT>();
                        // Looping backwards lets RemoveAt(i) drop unresolved names without
                        // shifting indices still to be visited. The result is reversed: names
                        // [A,B,C], all found, give [C,B,A].
                        for (int i = this.References.Count - 1; i >= 0; i--)
                        {
                            A2LNAMEDNODE namedNode = null;
                            switch (this.Type)
                            {
                                case A2LType.SUB_GROUP:
                                case A2LType.REF_GROUP:
                                    // A missing key leaves the out value null, so the name counts
                                    // as unresolved.
                                    project.GroupDict.TryGetValue(this.References[i], out A2LREFBASE grp);
                                    namedNode = grp;
                                    break;
                                case A2LType.SUB_FUNCTION:
                                case A2LType.FUNCTION_LIST:
                                    project.FuncDict.TryGetValue(this.References[i], out A2LREFBASE fnc);
                                    namedNode = fnc;
                                    break;
                                case A2LType.REF_MEASUREMENT:
                                case A2LType.IN_MEASUREMENT:
                                case A2LType.OUT_MEASUREMENT:
                                case A2LType.LOC_MEASUREMENT:
                                case A2LType.VIRTUAL:
                                    project.MeasDict.TryGetValue(this.References[i], out A2LMEASUREMENT meas);
                                    namedNode = meas;
                                    break;
                                case A2LType.REF_CHARACTERISTIC:
                                case A2LType.DEF_CHARACTERISTIC:
                                case A2LType.DEPENDENT_CHARACTERISTIC:
                                    project.CharDict.TryGetValue(this.References[i], out A2LRECORD_LAYOUT_REF characteristic);
                                    namedNode = characteristic;
                                    break;
                                // Virtual characteristic names resolve through the characteristic
                                // dictionary.
                                case A2LType.VIRTUAL_CHARACTERISTIC:
                                    project.CharDict.TryGetValue(this.References[i], out A2LRECORD_LAYOUT_REF virtChar);
                                    namedNode = virtChar;
                                    break;
                                // The measurement, characteristic and blob dictionaries are tried
                                // in that order, and the first hit wins.
                                case A2LType.BLOB:
                                case A2LType.AXIS:
                                    if (project.MeasDict.TryGetValue(this.References[i], out A2LMEASUREMENT measure))
                                        namedNode = measure;
                                    else if (project.CharDict.TryGetValue(this.References[i], out A2LRECORD_LAYOUT_REF charact))
                                        namedNode = charact;
                                    else if (project.BlobDict.TryGetValue(this.References[i], out A2LBLOB blob))
                                        namedNode = blob;
                                    break;
                                // For these types and any type not listed, a non-empty name list
                                // throws NotSupportedException carrying the type name.
                                case A2LType.UNIT:
                                case A2LType.USER_RIGHTS:
                                default: throw new System.NotSupportedException(this.Type.ToString());
                            }
                            // Unresolved names are removed from References itself, so a read
                            // permanently shortens the list: [A,X] with X unknown leaves [A].
                            if (namedNode != null)
                                mReferencedNodes.Add(namedNode);
                            else
                                mReferences.RemoveAt(i);
                        }
                    }
                }
                return mReferencedNodes;
            }
        }

        /// <summary>
        /// Every remaining parameter is a referenced name. If none remain, the method returns false
        /// and References stays unset.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            if (startIndex == parameterList.Count)
                return false;
            string[] refList = new string[parameterList.Count - startIndex];
            parameterList.CopyTo(startIndex, refList, 0, parameterList.Count - startIndex);
            this.References = new List<string>(refList);
            return true;
        }

        public void deleteNode(A2LNAMEDNODE node)
        {
            // Acts only if the name was present; List.Remove drops just its first occurrence. The
            // node then resets both caches and reports the change to the project.
            if (this.References?.Remove(node.Name) != true)
                return;
            this.mReferencedNodes = null;
            getParent<A2LREFBASE>()?.resetReferences();
            getParent<A2LPROJECT>()?.onModifiedUpward(A2LChangedType.Changed, this);
        }

        /// <summary>
        /// Reference sections carry no description text of their own.
        /// </summary>
        public string Description => null;
        public string DisplayName => Name;

        /// <summary>
        /// Only the count is reported, for example "\n2 references contained.".
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) => $"\n{this.ReferencedNodes.Count} references contained.";
    }
}
