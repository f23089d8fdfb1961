/*
 * Holds the data of a CANAPE_EXT block inside IF_DATA and fills it from the block's already
 * tokenized parameters. parseInternal reads a leading version number and then walks the remaining
 * tokens for LINK_MAP, DISPLAY and VIRTUAL_CONVERSION keywords. Each keyword is followed by a
 * fixed number of value tokens, which become a nested LinkMapType, DisplayType or VirtualConvType
 * object. The nested objects mark their members with XmlAttribute for XML serialization and use an
 * expandable converter, so a property grid can show their fields inline.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LCANAPE_EXT : A2LNODE
    {
        ushort _version;
        /// <summary>
        /// Stays null until a LINK_MAP keyword is parsed; _display and _virtConv likewise stay null
        /// until their own keyword appears.
        /// </summary>
        LinkMapType _linkMap;
        DisplayType _display;
        VirtualConvType _virtConv;

        internal A2LCANAPE_EXT(int startLine) : base(startLine) { }
        /// <summary>
        /// Used when the node is created as a child of an IF_DATA block: it records the parent,
        /// sets the node type to IF_DATA and stores the closing line, none of which the
        /// single-argument constructor sets.
        /// </summary>
        internal A2LCANAPE_EXT(A2LNODE parent, int startLine, int endLine) : base(startLine)
        {
            Parent = parent;
            Type = A2LType.IF_DATA;
            EndLine = endLine;
        }

        /// <summary>
        /// Version uses TCHexType as its type converter when shown or edited through a property
        /// grid.
        /// </summary>
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        public ushort Version
        {
            get { return _version; }
            set { _version = value; }
        }

        [Category("Data")]
        public LinkMapType LinkMap
        {
            get { return _linkMap; }
            set { _linkMap = value; }
        }

        [Category("Data")]
        public DisplayType Display
        {
            get { return _display; }
            set { _display = value; }
        }

        [Category("Data")]
        public VirtualConvType VirtualConversion
        {
            get { return _virtConv; }
            set { _virtConv = value; }
        }

        /// <summary>
        /// The getter always yields the text of A2LType.CANAPE_EXT, so a value given to the setter
        /// reaches the base but is not returned here; the property is read-only in editors and left
        /// out of XML.
        /// </summary>
        [ReadOnly(true)]
        [XmlIgnore]
        [Category("Data")]
        public sealed override string Name
        {
            get => A2LType.CANAPE_EXT.ToString();
            set => base.Name = value;
        }

        /// <summary>
        /// Tokens are consumed strictly in order through the shared index i. Example: the list 2,
        /// DISPLAY, 5, 0, 255 sets Version to 2, then DISPLAY takes the next three tokens as Color
        /// 5, Min 0 and Max 255, leaving i at 5 so the loop ends. The method returns true whenever
        /// it reaches the end of the list.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The first token must be the version; on an empty list this indexing throws.
            Version = (ushort)parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                // Tokens matching no keyword are skipped one at a time, because i has already
                // advanced and the switch has no default branch.
                switch (parameterList[i++])
                {
                    case "LINK_MAP":
                        // The eight values are read in initializer order, so the file's token
                        // order must match these assignments; if fewer than eight tokens remain,
                        // the list indexer throws ArgumentOutOfRangeException. A repeated LINK_MAP
                        // replaces the earlier object.
                        LinkMap = new LinkMapType
                        {
                            Name = parameterList[i++],
                            BaseAddress = (uint)parameterList[i++].parse2IntVal(),
                            BaseAddressExt = (ushort)parameterList[i++].parse2IntVal(),
                            IsAddressRelativeToDS = (ushort)parameterList[i++].parse2IntVal(),
                            OffsetSegment = (int)parameterList[i++].parse2IntVal(),
                            IsDataTypeValid = (ushort)parameterList[i++].parse2IntVal(),
                            DataTypEnum = (ushort)parameterList[i++].parse2IntVal(),
                            BitOffset = (ushort)parameterList[i++].parse2IntVal(),
                        };
                        break;

                    case "DISPLAY":
                        // Reads exactly three tokens: the colour as an integer, then minimum and
                        // maximum as doubles.
                        Display = new DisplayType
                        {
                            Color = (int)parameterList[i++].parse2IntVal(),
                            Min = parameterList[i++].parse2DoubleVal(false),
                            Max = parameterList[i++].parse2DoubleVal(false),
                        };
                        break;

                    case "VIRTUAL_CONVERSION":
                        // Only one token, the conversion name, follows this keyword; it is stored
                        // as text and not resolved to a conversion node here.
                        VirtualConversion = new VirtualConvType
                        {
                            Name = parameterList[i++]
                        };
                        break;

                }
            }

            return true;
        }


        /// <summary>
        /// Groups the LINK_MAP values; the expandable converter lets a property grid open it as a
        /// sub-tree of fields.
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class LinkMapType
        {
            string _name;
            uint _baseAddress;
            ushort _baseAddressExt;
            ushort _rel2ds;
            int _offsetSegment;
            ushort _isDataTypeValid;
            ushort _dataType;
            ushort _bitoffset;

            [XmlAttribute]
            public string Name
            {
                get { return _name; }
                set { _name = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint BaseAddress
            {
                get { return _baseAddress; }
                set { _baseAddress = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort BaseAddressExt
            {
                get { return _baseAddressExt; }
                set { _baseAddressExt = value; }
            }

            [XmlAttribute]
            public ushort IsAddressRelativeToDS
            {
                get { return _rel2ds; }
                set { _rel2ds = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public int OffsetSegment
            {
                get { return _offsetSegment; }
                set { _offsetSegment = value; }
            }

            [XmlAttribute]
            public ushort IsDataTypeValid
            {
                get { return _isDataTypeValid; }
                set { _isDataTypeValid = value; }
            }

            [XmlAttribute]
            public ushort DataTypEnum
            {
                get { return this._dataType; }
                set { this._dataType = value; }
            }

            [XmlAttribute]
            public ushort BitOffset
            {
                get { return _bitoffset; }
                set { _bitoffset = value; }
            }
        }


        /// <summary>
        /// Groups the DISPLAY values in the same expandable form.
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class DisplayType
        {
            int _color;
            double _min;
            double _max;

            [XmlAttribute]
            public int Color
            {
                get { return _color; }
                set { _color = value; }
            }

            [XmlAttribute]
            public double Min
            {
                get { return _min; }
                set { _min = value; }
            }

            [XmlAttribute]
            public double Max
            {
                get { return _max; }
                set { _max = value; }
            }
        }


        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class VirtualConvType
        {
            string _name;

            [XmlAttribute]
            public string Name
            {
                get { return _name; }
                set { _name = value; }
            }
        }
    }
}
