/*
 * Describes an XCP-on-USB transport read from an A2L parameter list. parseInternal reads five
 * fixed tokens (version, vendor ID, product ID, interface count, header length), then loops over
 * keywords for optional transport subcommands, the alternate setting and the interface string
 * descriptor. Version and OptionalTLCmds are inherited from A2LXCP_MEDIA. The copy constructor
 * passes the source to the base and copies this class's own fields. ToString builds a display
 * label from the interface descriptor.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_ON_USB : A2LXCP_MEDIA
    {
        internal A2LXCP_ON_USB(int startLine) : base(startLine)
        {
            // 0xFF matches the DefaultValue attribute, so XmlSerializer omits AlternateSettingNo
            // when the keyword never appears.
            AlternateSettingNo = 0xFF;
        }

        public A2LXCP_ON_USB(A2LXCP_ON_USB src) : base(src)
        {
            AlternateSettingNo = 0xFF;

            Version = src.Version;
            VendorID = src.VendorID;
            ProductID = src.ProductID;
            HeaderLen = src.HeaderLen;
            NumberOfIF = src.NumberOfIF;
            AlternateSettingNo = src.AlternateSettingNo;
            InterfaceDescriptor = src.InterfaceDescriptor;
        }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public ushort VendorID { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public ushort ProductID { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte NumberOfIF { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public XCP_HEADER_LEN HeaderLen { get; set; }

        [Category("Data")]
        [DefaultValue(typeof(byte), "0xFF")]
        [XmlAttribute]
        public byte AlternateSettingNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public string InterfaceDescriptor { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            // Each numeric value is clamped to the range of its field before narrowing; for
            // example, a vendor ID of 70000 becomes 65535.
            Version = (ushort)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)UInt16.MaxValue);
            VendorID = (ushort)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)UInt16.MaxValue);
            ProductID = (ushort)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)UInt16.MaxValue);
            NumberOfIF = (byte)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)Byte.MaxValue);
            // The header-length token has an 11-character prefix that is removed before the enum
            // lookup; a shorter token makes Substring throw.
            HeaderLen = this.parse2Enum<XCP_HEADER_LEN>(parameterList[paramIdx++].Substring(11), parser, false);

            // Each recognised keyword consumes the token after it as its value. Unrecognised
            // tokens are skipped one at a time through the default branch. The final entry is
            // never read as a keyword.
            while (paramIdx < parameterList.Count - 1)
                switch (parameterList[paramIdx++])
                {
                    // Optional TL_Subcommands
                    case A2LC_OPTIONAL_TL_SUBCMD:
                        // Every occurrence appends another entry, so repeated subcommands are all
                        // kept in file order.
                        OptionalTLCmds.Add(parameterList[paramIdx++]);
                        break;
                    case A2LC_ALTERNATE_SETTING_NO:
                        // A repeated keyword overwrites the earlier value, so the last one wins.
                        AlternateSettingNo = Math.Min((byte)parameterList[paramIdx++].parse2IntVal(), Byte.MaxValue);
                        break;
                    case A2LC_INTERFACE_STRING_DESCRIPTOR:
                        {
                            InterfaceDescriptor = parameterList[paramIdx++];
                            break;
                        }
                    default:
                        break;
                }
            return true;
        }

        public override string ToString()
        {
            // A null or empty descriptor is shown as "unknown", and the label spans two lines
            // because of the embedded newline.
            return "XCPonUSB, (" + (string.IsNullOrEmpty(InterfaceDescriptor) ? "unknown" : InterfaceDescriptor) + ")\n(currently not supported)";
        }
    }
}
