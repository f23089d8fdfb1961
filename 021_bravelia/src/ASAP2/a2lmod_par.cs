/*
 * Holds the module-wide parameters of an A2L file: descriptive strings, interface count, EPK data,
 * calibration offset and named system constants. parseInternal fills them from key/value token
 * pairs and, when parsing is not strict, turns memory segment blocks into A2LMEMORY_LAYOUT
 * children. MapAddress translates addresses through the XCP or CCP mappings below child memory
 * segments. After parsing, buildInternalReferences feeds the formulas of formula-based conversion
 * methods, and the system constants they use, into the project's formula dictionary and builds it.
 */
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml.Serialization;
using System.Linq;
using System.Drawing.Design;

namespace bravelia.ASAP2
{
    public sealed class A2LMOD_PAR : A2LNODE, IA2LDescription, IA2LDependent
    {
        string mDescr;
        string mVersion, mSupplier, mCustomer, mCustomerNo;
        string mUser, mPhoneNo;
        string mECU, mCPUType;
        int mNoOfInterfaces;
        string mEPK;
        uint mEPKAddr, mEcuCalOffset;

        internal A2LMOD_PAR(int startLine) : base(startLine)
        {
            // The values -1 and 0xFFFFFFFF mark the interface count and EPK address as not given.
            // They match the DefaultValue attributes, so XML serialization leaves unset values
            // out.
            mNoOfInterfaces = -1;
            mEPKAddr = 0xFFFFFFFF;
            mSystemConstants = new Dictionary<string, string>();
            // Constant names are compared case-sensitively under strict parsing and
            // case-insensitively otherwise.
            mSystemConstants = new Dictionary<string, string>(Settings.Default.StrictParsing ? System.StringComparer.Ordinal : System.StringComparer.OrdinalIgnoreCase);
        }

        [Category("Data"), XmlAttribute, Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description { get => mDescr; set => mDescr = value; }

        [Category("Data"), XmlAttribute]
        public string Version { get => mVersion; set => mVersion = value; }

        [Category("Data"), XmlAttribute, Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Supplier { get => mSupplier; set => mSupplier = value; }

        [Category("Data"), XmlAttribute, Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Customer { get => mCustomer; set => mCustomer = value; }

        [Category("Data"), XmlAttribute]
        public string CustomerNo { get => mCustomerNo; set => mCustomerNo = value; }

        [Category("Data"), XmlAttribute]
        public string User { get => mUser; set => mUser = value; }

        [Category("Data"), XmlAttribute]
        public string PhoneNo { get => mPhoneNo; set => mPhoneNo = value; }

        [Category("Data"), XmlAttribute]
        public string ECU { get => mECU; set => mECU = value; }

        [Category("Data"), XmlAttribute]
        public string CPU { get => mCPUType; set => mCPUType = value; }

        [Category("Data"), XmlAttribute, DefaultValue(-1)]
        public int NoOfInterfaces { get => mNoOfInterfaces; set => mNoOfInterfaces = value; }

        [Category("Data"), XmlAttribute]
        public string EPK { get => mEPK; set => mEPK = value; }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint EPKAddress { get => mEPKAddr; set => mEPKAddr = value; }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0")]
        public uint ECUCalibrationOffset { get => mEcuCalOffset; set => mEcuCalOffset = value; }

        readonly Dictionary<string, string> mSystemConstants;
        [XmlIgnore, Category("Data")]
        public Dictionary<string, string> SystemConstants => mSystemConstants;

        /// <summary>
        /// SystemConstants is XmlIgnore, so this hidden proxy is the member the XML serializer
        /// sees; its setter hands the existing dictionary to the proxy's getDict.
        /// </summary>
        [Browsable(false)]
        public DictionaryProxy<string, string> SystemConstants_ { get => new DictionaryProxy<string, string>(SystemConstants); set => value.getDict(SystemConstants); }

        /// <summary>
        /// After the description, tokens are read as key/value pairs. The loop needs at least two
        /// tokens left, so a lone trailing token is ignored.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Description = parameterList[i++].unescapeStr();

            while (i < parameterList.Count - 1)
            {
                var key = parameterList[i++];
                var val = parameterList[i++];
                string define;

                switch (key)
                {
                    case A2LC_Version: Version = val; break;
                    case A2LC_Supplier: Supplier = val; break;
                    case A2LC_Customer: Customer = val; break;
                    case A2LC_CustomerNo: CustomerNo = val; break;
                    case A2LC_User: User = val; break;
                    case A2LC_PhoneNo: PhoneNo = val; break;
                    case A2LC_Ecu: ECU = val; break;
                    case A2LC_CpuType: CPU = val; break;
                    case A2LC_NoOfIFs: NoOfInterfaces = (int)val.parse2IntVal(); break;
                    case A2LC_Epk: EPK = val; break;
                    case A2LC_AddrEpk: EPKAddress = (uint)val.parse2IntVal(); break;
                    case A2LC_EcuCalOffs: ECUCalibrationOffset = (uint)val.parse2IntVal(); break;

                    // A system constant spans three tokens: keyword, name and value. An empty
                    // value draws a warning but is still stored, and a repeated name overwrites
                    // the earlier value.
                    case A2LC_SysConst:
                        define = parameterList[i++];
                        if (string.IsNullOrEmpty(define))
                            parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Resources.strEmptySystemConstant, val)));
                        SystemConstants[val] = define;
                        break;

                    // Under strict parsing the keyword is skipped together with the token already
                    // read as its value.
                    case "MEMORY_SEGMENT":
                        if (Settings.Default.StrictParsing)
                            break;

                        if (Childs == null)
                            Childs = new List<A2LNODE>();
                        // Steps back to the first data token, already read as the value, so the layout
                        // constructor starts on the segment's own data and advances i past what it reads.
                        i--;
                        var mem = new A2LMEMORY_LAYOUT(parser, StartLine, parameterList, ref i);
                        Childs.Add(mem);
                        i -= 2;
                        break;

                    // An unknown key gives back the token read as its value, so the loop moves on
                    // by one token and tries that token as the next key.
                    default:
                        i--;
                        break;
                }
            }

            return true;
        }

        /// <summary>
        /// Searches child memory segments in order and uses the first XCP mapping (or CCP mapping
        /// when useXCP is false) whose range holds the address. The offset is destination minus
        /// source; it is added going forward and subtracted when revert is set.
        /// </summary>
        public uint MapAddress(uint address, bool useXCP = true, bool revert = false)
        {
            long offset = 0L;
            // The value uint.MaxValue, the same as the EPK address default, comes back unchanged.
            // An address no mapping covers is also returned unchanged, since the offset stays 0.
            if (address == uint.MaxValue)
                return address;

            foreach (var seg in enumChildNodes<A2LMEMORY_SEGMENT>())
            {
                if (useXCP)
                {
                    var list = seg.getNodeList<A2LXCP_ADDRESS_MAPPING>(true);
                    // When reverting, the address is matched against the destination range. For
                    // example, SrcAddress 0x80000000, DstAddress 0xA0000000 and Length 0x1000 give
                    // offset 0x20000000, so 0x80000010 maps to 0xA0000010, and reverting
                    // 0xA0000010 gives 0x80000010.
                    var x = revert ?
                            list.FirstOrDefault(x1 => ((address >= x1.DstAddress) && (address < x1.DstAddress + x1.Length))) :
                            list.FirstOrDefault(x1 => ((address >= x1.SrcAddress) && (address < x1.SrcAddress + x1.Length)));

                    if (x == null)
                        continue;
                    offset = (long)x.DstAddress - (long)x.SrcAddress;
                    break;
                }
                else
                {
                    var list = seg.getNodeList<A2LCCP_ADDRESS_MAPPING>(true);
                    var key = revert ?
                              list.FirstOrDefault(x1 => (address >= x1.MapAddress) && (address < x1.MapAddress + x1.Length)) :
                              list.FirstOrDefault(x1 => (address >= x1.BaseAddress) && (address < x1.BaseAddress + x1.Length));

                    if (key != null)
                    {
                        // CCP mappings treat BaseAddress as the source and MapAddress as the
                        // destination, with the same offset rule.
                        offset = (long)key.MapAddress - (long)key.BaseAddress;
                        break;
                    }
                }
            }

            return revert ? address - (uint)offset : address + (uint)offset;
        }

        string IA2LDescription.DisplayName => Type.ToString();

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);

        /// <summary>
        /// Gathers each FORM conversion method's formula. A missing or empty formula is reported as
        /// an error and left out.
        /// </summary>
        void IA2LDependent.buildInternalReferences(A2LParser parser)
        {
            var sysConstants = new Dictionary<string, string>();
            var list = new List<A2LFORMULA>();
            foreach (A2LCOMPU_METHOD compu in parser.Project.CompDict.Values)
            {
                if (compu.ConversionType == CONVERSION_TYPE.FORM)
                {
                    var form = compu.getNode<A2LFORMULA>(false);
                    if (form == null)
                        parser.onParserMessage(new ParserEventArgs(compu, MessageType.Error, Properties.Resources.strMissingFormula));
                    else if (string.IsNullOrEmpty(form.Formula))
                        parser.onParserMessage(new ParserEventArgs(compu, MessageType.Error, Properties.Resources.strUndefinedFormula));
                    else
                    {
                        list.Add(form);
                        // A constant is picked when its name occurs anywhere in the formula text,
                        // so a name that is part of a longer identifier also matches.
                        foreach (var sc in SystemConstants.Where(x => form.Formula.Contains(x.Key)))
                            sysConstants[sc.Key] = sc.Value;
                    }
                }
            }
            // With no usable formula, the formula dictionary is neither filled nor built.
            if (list.Count == 0)
                return;

            // The used constants are added before the formulas, but the build then receives the
            // full set of system constants.
            foreach (var sc in sysConstants)
                parser.Project.FormulaDict.add(parser, sc.Key, sc.Value);

            foreach (A2LFORMULA form in list)
                parser.Project.FormulaDict.add(parser, form);

            parser.Project.FormulaDict.buildAssembly(parser, SystemConstants);
        }
    }
}
