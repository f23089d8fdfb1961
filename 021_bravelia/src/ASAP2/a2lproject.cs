/*
 * Models the root of a parsed A2L project: it holds the project name and description, a header
 * node, lookup dictionaries for the project's objects, and events for description add-ons and
 * model changes. The parser fills the name and description through parseInternal. Once parsing
 * ends, the parser calls onParsingFinished, which turns every INSTANCE in each module into
 * concrete measurement, characteristic, axis or blob nodes. For arrays, it makes one node per
 * element, each with an indexed name and its own address. A2LHEADER parses the project header's
 * comment and its optional version and project-number entries.
 */
using bravelia.ASAP2.Formulas;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{

    /// <summary>
    /// The type dictionaries are exposed with internal setters, so code elsewhere in the assembly
    /// fills them; the class itself only reads modules and instances.
    /// </summary>
    public sealed class A2LPROJECT : A2LNAMEDNODE, IA2LDescription, IA2LParserFinished, IHaveModifications
    {
        /// <summary>
        /// Every project gets an A2LHEADER child at construction, with the same start line, before
        /// any parsing happens.
        /// </summary>
        internal A2LPROJECT(int startLine) : base(startLine) { addChild(new A2LHEADER(startLine), false); }
        #region Properties

        #region Data

        /// <summary>Gets/Sets the node's additional description/comment</summary> 
        [XmlAttribute]
        [Category("Data")]
        [Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get; set; }

        /// <summary>Gets the A2LMEASUREMENT dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LMEASUREMENT dictionary.")]
        public IDictionary<string, A2LMEASUREMENT> MeasDict { get; internal set; }

        /// <summary>Gets the A2LCHARACTERISTIC dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LCHARACTERISTIC dictionary.")]
        public IDictionary<string, A2LRECORD_LAYOUT_REF> CharDict { get; internal set; }

        /// <summary>Gets the A2LFUNCTION dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LFUNCTION dictionary.")]
        public IDictionary<string, A2LREFBASE> FuncDict { get; internal set; }

        /// <summary>Gets the A2LGROUP dictionary. </summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LGROUP dictionary.")]
        public IDictionary<string, A2LREFBASE> GroupDict { get; internal set; }

        /// <summary>Gets the A2LCOMPU_METHOD dictionary.</summary>
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LCOMPU_METHOD dictionary.")]
        public IDictionary<string, A2LCOMPU_METHOD> CompDict { get; internal set; }

        /// <summary>Gets the A2LRECORD_LAYOUT dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LRECORD_LAYOUT dictionary.")]
        public IDictionary<string, A2LRECORD_LAYOUT> RecLayDict { get; internal set; }

        /// <summary>Gets the A2LCOMPU_TAB dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LCOMPU_TAB dictionary.")]
        public IDictionary<string, A2LCOMPU_TAB> CompTabDict { get; internal set; }

        /// <summary>Gets the A2LCOMPU_VTAB dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LCOMPU_VTAB dictionary.")]
        public IDictionary<string, A2LCOMPU_VTAB> CompVTabDict { get; internal set; }

        /// <summary>Gets the A2LCOMPU_VTABRANGE dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LCOMPU_VTABRANGE dictionary.")]
        public IDictionary<string, A2LCOMPU_VTAB_RANGE> CompVTabRangeDict { get; internal set; }

        /// <summary>Gets the A2LUNIT dictionary.</summary>
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LUNIT dictionary.")]
        public IDictionary<string, A2LUNIT> UnitDict { get; internal set; }

        /// <summary>Gets the A2LVIRTUAL dictionary.</summary>
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LVIRTUAL dictionary.")]
        public IDictionary<string, A2LVIRTUAL> VirtualDict { get; internal set; }

        /// <summary>Gets the A2LBLOB dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LBLOB dictionary.")]
        public IDictionary<string, A2LBLOB> BlobDict { get; internal set; }

        /// <summary>Gets the A2LTYPEDEF dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LTYPEDEF dictionary.")]
        public IDictionary<string, A2LTYPEDEF> TypeDefDict { get; internal set; }

        /// <summary>Gets the A2LINSTANCE dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LINSTANCE dictionary.")]
        public IDictionary<string, A2LINSTANCE> InstanceDict { get; internal set; }

        /// <summary>Gets the A2TRANSFORMER dictionary.</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2TRANSFORMER dictionary.")]
        public IDictionary<string, A2LTRANSFORMER> TransformerDict { get; internal set; }

        /// <summary>Gets the A2LFormula dictionary (Contains an instance of A2LFormula for each SYSTEM_CONSTANT, FORMULA/FORMULA_INV).</summary> 
        [Category("Data")]
        [XmlIgnore]
        [Description("The A2LFormula dictionary (Contains an instance of A2LFormula for each SYSTEM_CONSTANT, FORMULA/FORMULA_INV).")]
        public A2LFormulaDict FormulaDict { get; internal set; }
        #endregion
        #endregion

        #region Methods

        /// <summary>
        /// Expects at least two tokens from startIndex: the project name and then its escaped
        /// description; fewer raise an index exception from the list.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            Name = parameterList[startIndex];
            Description = parameterList[startIndex + 1].unescapeStr();
            return true;
        }

        /// <summary>
        /// Returns null when nobody subscribes. Otherwise it raises the event with the node as
        /// sender and returns whatever the handlers left in DescriptionAddition; all handlers share
        /// one args object, so a later handler can overwrite an earlier one's text.
        /// </summary>
        internal string getAdditiveDescription(A2LNODE node)
        {
            if (GetAdditiveDescription == null) { return null; }
            var e = new AdditiveDescriptionEventArgs();
            GetAdditiveDescription(node, e);
            return e.DescriptionAddition;
        }

        /// <summary>Gets the symbol names of all non-instanced memory references.</summary>
        public HashSet<string> GetSymbols()
        {
            // The HashSet drops duplicates, so two address nodes resolving to the same symbol name
            // yield one entry.
            var m = new HashSet<string>();
            var mods = getNodeList<A2LMODULE>(false);
            foreach (A2LMODULE mod in mods)
            {
                // for each module add all memory references (A2LADDRESS elements)
                var adrs = mod.enumChildNodes<A2LADDRESS>();
                foreach (A2LADDRESS mr in adrs)
                {
                    if (!mr.IsInstanced)
                    {
                        // Instanced nodes are excluded, so elements generated by buildInstances
                        // never appear here; the offset output is discarded and only the name is
                        // kept.
                        m.Add(mr.getSymbolNameAndOffset(out int _));
                    }
                }
            }

            return m;
        }

        /// <summary>
        /// Uses the project's own Description as the base text.
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
            => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);


        /// <summary>
        /// Bubbles a change of a single node up to subscribers of the project-level event.
        /// </summary>
        /// <summary>
        /// A project just read counts as unchanged.
        /// </summary>
        void IHaveModifications.ResetModificationFlag(A2LParser parser) => ChangedType = A2LChangedType.None;

        /// <summary>
        /// Raises ModelChanged with the project as sender for a single changed node; nothing
        /// happens when there are no subscribers.
        /// </summary>
        internal void onModifiedUpward(A2LChangedType t, A2LNODE cause) =>
            ModelChanged?.Invoke(this, new ModelChangedEventArgs(t, cause));

        /// <summary>
        /// Same as above for a batch of nodes, so subscribers get one event instead of one per
        /// node.
        /// </summary>
        internal void onModifiedUpward(A2LChangedType t, IEnumerable<A2LNODE> list) =>
           ModelChanged?.Invoke(this, new ModelChangedEventArgs(t, list));


        /// <summary>
        /// Runs only after the whole file is read, because instances refer to typedefs that may be
        /// declared later in the file.
        /// </summary>
        void IA2LParserFinished.onParsingFinished(A2LParser parser) => buildInstances(parser);

        /// <summary>
        /// For every module, this expands each instance into address nodes and appends them to that
        /// module's children.
        /// </summary>
        private void buildInstances(A2LParser parser)
        {
            // build instances
            foreach (A2LMODULE mod in getNodeList<A2LMODULE>(false))
            {
                foreach (A2LINSTANCE inst in mod.getNodeList<A2LINSTANCE>(false))
                {
                    // An instance whose typedef cannot be resolved produces a warning and no
                    // nodes; parsing still succeeds.
                    A2LTYPEDEF td = inst.RefTypedef;
                    if (td == null)
                    {
                        parser.onParserMessage(new ParserEventArgs(inst, MessageType.Warning, string.Format(ASAP2.Properties.Resources.strMissingTypedef, inst.TypedefName)));
                        continue;
                    }

                    // INSTANCES / ARRAYS
                    int num_elems = 1;
                    // Stays null for a scalar instance, so the single generated node keeps its
                    // name and address as the constructor set them.
                    int[] matdims = null;

                    if (inst.MatrixDim != null)
                    {
                        // num_elems is the product of all dimensions; for MatrixDim {2,3} that is
                        // 6, and a zero dimension yields 0 nodes.
                        foreach (int dim in inst.MatrixDim) { num_elems *= dim; }
                        // The index counter starts at all zeros, giving the first element the
                        // suffix "[0]" or "[0][0]".
                        matdims = new int[inst.MatrixDim.Length];
                    }

                    A2LADDRESS a2l;
                    // One node per array element; element arr sits arr node-sizes past the
                    // instance address.
                    for (int arr = 0; arr < num_elems; arr++)
                    {
                        // A typedef of any other kind is skipped for every element, since td does
                        // not change inside the loop.
                        if (td is A2LTYPEDEF_BLOB) { a2l = new A2LBLOB(mod, inst, (A2LTYPEDEF_BLOB)td); }
                        else if (td is A2LTYPEDEF_MEASUREMENT) { a2l = new A2LMEASUREMENT(mod, inst, (A2LTYPEDEF_MEASUREMENT)td); }
                        else if (td is A2LTYPEDEF_AXIS) { a2l = new A2LAXIS_PTS(mod, inst, (A2LTYPEDEF_AXIS)td); }
                        else if (td is A2LTYPEDEF_CHARACTERISTIC) { a2l = new A2LCHARACTERISTIC(mod, inst, (A2LTYPEDEF_CHARACTERISTIC)td); }
                        else { continue; }

                        // Handle arrays / matrices
                        if (matdims != null)
                        {
                            var sb = new System.Text.StringBuilder();
                            // The suffix is built from the current counter, so with MatrixDim
                            // {2,3} the names run X[0][0], X[0][1], X[0][2], X[1][0] and so on.
                            for (int mati = 0; mati < matdims.Length; mati++) { sb.Append($"[{matdims[mati]}]"); }
                            a2l.Name += sb.ToString();
                            // The address uses the flat element index, not the counter. With
                            // Address 0x100, a size of 4 and arr 4, the address is 0x110; this
                            // assumes each node's getMemorySize is the element stride.
                            a2l.Address = (uint)(inst.Address + arr * a2l.getMemorySize()); // update offset for next node (to be inserted later)

                            // increment matdims for next node
                            for (int i = matdims.Length - 1; i >= 0; i--)
                            {
                                // The counter advances like an odometer: the last index rolls over
                                // to 0 and carries left. For {2,3}, [0][2] becomes [1][0].
                                if (matdims[i] == inst.MatrixDim[i] - 1) { matdims[i] = 0; }
                                else { matdims[i]++; break; }
                            }
                        }

                        // Generated nodes go directly into the module's child collection.
                        mod.Childs.Add(a2l);
                    } // instance/array loop
                }
            } // moudule loop
        }
        #endregion

        #region Events
        /// <summary>Event for notification of changed description by child objects (conversion, ...)</summary>
        public event EventHandler<AdditiveDescriptionEventArgs> GetAdditiveDescription;

        /// <summary>Event is fired after any modifigation of any child node.</summary>
        public event EventHandler<ModelChangedEventArgs> ModelChanged;
        #endregion
    }

    /// <summary>
    /// Holds the project header: a required comment plus optional version and project-number
    /// values.
    /// </summary>
    public sealed class A2LHEADER : A2LNODE
    {
        internal A2LHEADER(int startLine) : base(startLine) { }

        #region Properties

        /// <summary>Gets the additional comment</summary> 
        [XmlAttribute]
        [Category("Data")]
        [Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Comment { get; set; }

        /// <summary>Gets the version of A2L Database</summary>
        [XmlAttribute]
        [Category("Data")]
        [Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string VERSION { get; set; }

        /// <summary>Gets the project number/identifier</summary>
        [XmlAttribute]
        [Category("Data")]
        public string PROJECT_NO { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Tokens are the comment, then keyword/value pairs; any keyword that does not match the
        /// two handled keywords is ignored.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var idx = startIndex;
            // Comment is a mandatory parameters, flagged and stored directly
            Comment = parameterList[idx++];

            // get other possible sub nodes
            while (idx < parameterList.Count - 1)
            {
                // The loop condition makes sure two tokens remain, so both reads stay inside the
                // list; a lone trailing token is never read.
                var signature = parameterList[idx++];
                string val = parameterList[idx++];

                switch (signature)
                {
                    case A2LC_Version:
                        VERSION = val;
                        break;
                    case A2LC_ProjectNo:
                        PROJECT_NO = val;
                        break;
                    default: // otherwise skip the unknown entry
                        // Moving back one token lets the value slot be tried as a keyword. For
                        // tokens [comment, X, VERSION, 1.0], the pair (X, VERSION) is rejected,
                        // and the next pass reads (VERSION, 1.0).
                        idx--;  // the value could be the next signature
                        break;
                }
            }
            // Always reports success; a header with only a comment is valid, and VERSION and
            // PROJECT_NO stay null.
            return true;
        }
        #endregion
    }

}
