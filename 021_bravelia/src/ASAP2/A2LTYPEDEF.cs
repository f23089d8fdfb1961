/*
 * Models ASAP2 type definitions that share a name and description, and lets a definition find the
 * nodes that use it. The abstract base reads the first two tokens as name and description. The
 * derived blob and structure types call that first and then continue from the third token with
 * their own size and keyword options. getRefNodes searches the surrounding project for instances
 * and structure components whose RefTypedef is this object. A2LTYPEDEF_CONVERSION_REF adds
 * conversion, unit, byte order, limit and format properties but does no parsing of its own.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class A2LTYPEDEF : A2LNAMEDNODE, IA2LDescription
    {
        string _description;

        protected A2LTYPEDEF(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Category("Data")]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get => _description; set => _description = value; }


        /// <summary>
        /// Consumes exactly two tokens. Derived parsers depend on that count because they restart
        /// at startIndex + 2 instead of receiving an index back.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;

            Name = parameterList[i++];
            // The description passes through unescapeStr before it is stored, while the name is
            // stored as read.
            Description = parameterList[i++].unescapeStr();

            return true;
        }


        /// <summary>
        /// Get Description of instance
        /// </summary>
        /// <param name="addUserObjects">If true, add information from user objects</param>
        /// <returns>A multi-line string with all information</returns>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Delegates to the overload that takes the text explicitly, passing this typedef's
            // Description.
            return this.getDescriptionAndAnnotation(this.Description, addUserObjects, maxLines);
        }


        /// <summary>
        /// Collects users in two passes: first the project instances whose RefTypedef is this
        /// object, then the components of structure typedefs lying directly under each module. Only
        /// direct children are examined, so a component is found only when its structure sits
        /// immediately in a module and the component sits immediately in that structure.
        /// </summary>
        public sealed override A2LNODE[] getRefNodes()
        {
            A2LPROJECT a2lProject = this.getParent<A2LPROJECT>();

            List<A2LNODE> list = new List<A2LNODE>();

            foreach (A2LINSTANCE inst in a2lProject.InstanceDict.Values)
            {
                if (inst.RefTypedef == this)
                    list.Add(inst);
            }

            foreach (A2LMODULE module in a2lProject.getNodeList<A2LMODULE>(false))
            {
                foreach (A2LNODE node in module.Childs)
                {
                    // A2LTYPEDEF_STRUCTURE derives from A2LTYPEDEF_BLOB, so this test matches
                    // structures only and passes over plain blobs.
                    if (node is A2LTYPEDEF_STRUCTURE)
                    {
                        foreach (A2LNODE childNode in node.Childs)
                        {
                            if (childNode is A2LSTRUCTURE_COMPONENT && ((A2LSTRUCTURE_COMPONENT)childNode).RefTypedef == this)
                                list.Add(childNode);
                        }
                    }
                }
            }

            return list.ToArray();
        }
    }

    /// <summary>
    /// A type definition carrying a size and an optional address type.
    /// </summary>
    public class A2LTYPEDEF_BLOB : A2LTYPEDEF
    {
        uint _size;
        ADDR_TYPE _addrType;

        internal A2LTYPEDEF_BLOB(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint Size
        {
            get { return _size; }
            set { _size = value; }
        }

        /// <summary>
        /// XML serialization omits this attribute when its value equals DIRECT.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(ADDR_TYPE.DIRECT)]
        public ADDR_TYPE AddrType
        {
            get { return _addrType; }
            set { _addrType = value; }
        }

        /// <summary>
        /// Example: name, description, 16, ADDRESS_TYPE, PBYTE gives Size 16 from the third token,
        /// after which the loop finds ADDRESS_TYPE and converts PBYTE to the enum. If ADDRESS_TYPE
        /// is the last token, reading its value throws.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);

            // The base has consumed name and description, so this offset must stay in step with
            // the number of tokens the base reads.
            int i = startIndex + 2; // skip name, description,

            Size = (uint)parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                // optional items
                if (parameterList[i++] == A2LC_ADDRESS_TYPE)
                {
                    AddrType = this.parse2Enum<ADDR_TYPE>(parameterList[i++], parser, false);
                    continue;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Parses in two passes over the same tokens. The blob parser first takes the size and address
    /// type, then this class rescans from the size token for its own keywords, and each pass
    /// ignores the keywords it does not know.
    /// </summary>
    public sealed class A2LTYPEDEF_STRUCTURE : A2LTYPEDEF_BLOB
    {
        bool _consistentExchange;
        string _symbolTypeLink;

        internal A2LTYPEDEF_STRUCTURE(int startLine) : base(startLine) { }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(false)]
        public bool ConsistentExchange
        {
            get { return _consistentExchange; }
            set { _consistentExchange = value; }
        }

        [XmlAttribute]
        [Category("Data.Link")]
        public string SymbolTypeLink
        {
            get { return _symbolTypeLink; }
            set { _symbolTypeLink = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);

            int i = startIndex + 2; // skip name, description,

            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_CONSISTENT_EXCHANGE:
                        // The keyword alone sets the flag; it has no value token.
                        this.ConsistentExchange = true;
                        break;

                    case A2LC_SymbolTypeLink:
                        // Takes the next token as the link text.
                        this.SymbolTypeLink = parameterList[i++];
                        break;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Each property carries a TypeConverter and XmlAttribute, so it appears in property editors
    /// and is serialized as an XML attribute; derived typedefs are responsible for filling these
    /// values.
    /// </summary>
    public abstract class A2LTYPEDEF_CONVERSION_REF : A2LTYPEDEF
    {
        string _conversion;
        string _physUnit;
        BYTEORDER_TYPE _byteOrder;
        double _lowerLimit;
        double _upperLimit;
        string _format;

        protected A2LTYPEDEF_CONVERSION_REF(int startLine) : base(startLine) { }

        [TypeConverter(typeof(TCConversionRef))]
        [XmlAttribute]
        [Category("Data")]
        public string Conversion { get => _conversion; set => _conversion = value; }

        [TypeConverter(typeof(TCUnitRef))]
        [XmlAttribute]
        [Category("Data")]
        public string PhysUnit { get => _physUnit; set => _physUnit = value; }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCByteOrderWithNotSet))]
        public BYTEORDER_TYPE ByteOrder { get => _byteOrder; set => _byteOrder = value; }

        [XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimit { get => _lowerLimit; set => _lowerLimit = value; }

        [XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimit { get => _upperLimit; set => _upperLimit = value; }

        [TypeConverter(typeof(TCFormatRef))]
        [XmlAttribute]
        [Category("Data")]
        public string Format { get => _format; set => _format = value; }
    }
}
