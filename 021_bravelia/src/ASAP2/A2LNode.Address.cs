/*
 * Holds the data shared by ASAP2 nodes that sit at a memory location: description, address and
 * extension, refresh rate, calibration access, and symbol and model links. A node is either parsed
 * from a file, taking its start line and its name and description from the parameter list, or
 * built from an A2LINSTANCE, copying that instance's fields. The instance path passes int.MaxValue
 * - 1 as the start line, and IsInstanced tests for that value. addFromInstance then sets the type,
 * makes the module the parent and copies the typedef's children. getSymbolNameAndOffset picks the
 * symbol to look up from SymbolLink, a CANAPE_EXT link map, or the node's Name.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    /// <summary>
    /// The expandable converter lets a property grid unfold this node's properties in place.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public abstract class A2LADDRESS : A2LNAMEDNODE, IA2LDescription
    {
        protected string mDisplayName;

        /// <summary>
        /// Each derived node type reports how many bytes it occupies at Address.
        /// </summary>
        public abstract int getMemorySize();

        internal A2LADDRESS(int startLine) : base(startLine)
        {
            mDisplayName = string.Empty;
            // Address starts at uint.MaxValue until parsing or an instance sets it.
            Address = uint.MaxValue;
            MaxRefreshUnit = ScalingUnits.NotSet;
        }

        /// <summary>
        /// The start line int.MaxValue - 1 is the value IsInstanced checks for. A null instance
        /// throws on instance.Name after RefInstance has already been assigned.
        /// </summary>
        protected A2LADDRESS(A2LMODULE module, A2LINSTANCE instance) : base(int.MaxValue - 1)
        {
            mDisplayName = string.Empty;
            Address = uint.MaxValue;
            MaxRefreshUnit = ScalingUnits.NotSet;
            RefInstance = instance;
            Name = instance.Name;
            Description = instance.Description;
            Address = instance.Address;
            AddressExtension = instance.AddressExtension;
            // The raw field is copied rather than DisplayName, so an unset display name stays
            // empty and falls back to this node's Name.
            mDisplayName = instance.mDisplayName;
            MaxRefreshRate = instance.MaxRefreshRate;
            MaxRefreshUnit = instance.MaxRefreshUnit;
        }

        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor)), XmlAttribute, Category("Data"), DefaultValue(null)]
        public string Description { get; set; }

        [XmlAttribute, TypeConverter(typeof(bravelia.Helpers.TCHexType)), Category("Data")]
        public uint Address { get; set; }

        [XmlAttribute, DefaultValue(0), Category("Data")]
        public int AddressExtension { get; set; }

        [TypeConverter(typeof(System.ComponentModel.EnumConverter)), XmlAttribute, Category("Data"), DefaultValue(ScalingUnits.NotSet)]
        public ScalingUnits MaxRefreshUnit { get; set; }

        [XmlAttribute, DefaultValue(0), Category("Data")]
        public int MaxRefreshRate { get; set; }

        [XmlAttribute, DefaultValue(CALIBRATION_ACCESS.NotSet), Category("Data")]
        public CALIBRATION_ACCESS CalibAccess { get; set; }

        [XmlAttribute, Category("Data.Link")]
        public string SymbolLink { get; set; }

        [XmlAttribute, DefaultValue(0), Category("Data.Link")]
        public int SymbolOffset { get; set; }

        [XmlAttribute, Category("Data.Link")]
        public string ModelLink { get; set; }

        [XmlAttribute, Description("If not explicitly set, the value from Name is taken."), System.ComponentModel.Browsable(true)]
        public sealed override string DisplayName
        {
            // Only string.Empty triggers the fallback to Name; setting null makes the getter
            // return null.
            get => mDisplayName == string.Empty ? Name : mDisplayName;
            set => mDisplayName = value;
        }

        [XmlIgnore, Category("Navigation")]
        public A2LINSTANCE RefInstance { get; private set; }

        /// <summary>
        /// This is true for nodes built by the instance constructor, or for any node whose start
        /// line happens to equal this value.
        /// </summary>
        public sealed override bool IsInstanced => StartLine == int.MaxValue - 1;

        /// <summary>
        /// Expects at least two entries from startIndex, the name and then the escaped description;
        /// fewer throws ArgumentOutOfRangeException. It always returns true.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            Name = parameterList[index++];
            Description = parameterList[index++].unescapeStr();
            return true;
        }

        /// <summary>
        /// Checks in priority order: an explicit SymbolLink with SymbolOffset, then a CANAPE_EXT
        /// child's LinkMap name, then Name with offset 0.
        /// </summary>
        internal string getSymbolNameAndOffset(out int offset)
        {
            offset = 0;
            string symbName = Name;
            if (!string.IsNullOrEmpty(SymbolLink))
            {
                offset = SymbolOffset;
                symbName = SymbolLink;
            }
            else
            {
                var capExt = this.getNode<A2LCANAPE_EXT>(false);
                if (capExt != null)
                {
                    if (!string.IsNullOrEmpty(capExt.LinkMap?.Name))
                    {
                        symbName = capExt.LinkMap.Name;
                        // BitOffset is converted to whole bytes, so a BitOffset of 20 gives an
                        // offset of 2.
                        offset = (int)(capExt.LinkMap.BitOffset / 8);
                    }
                }
            }
            return symbName;
        }

        protected void addFromInstance(A2LMODULE module, A2LType type, A2LTYPEDEF typedef)
        {
            Type = type;
            Parent = module;
            // The typedef's child list is appended to this node's list, which is created first if
            // absent; a typedef with no children adds nothing.
            if (typedef.Childs != null)
            {
                if (Childs == null)
                    Childs = new List<A2LNODE>();
                Childs.AddRange(typedef.Childs);
            }
        }
        /// <summary>
        /// Passes this node's Description to the shared helper that merges it with annotations.
        /// </summary>
        public virtual string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
    }
}
