/*
 * Base class for USB endpoint descriptions. Its subclasses add only constructors, so all of them
 * share these fields and this parser. parseInternal reads six fixed tokens in order (number,
 * transfer type, max packet size, poll interval, packing, alignment) and then scans the rest for
 * an optional recommended host buffer size.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public abstract class A2LXCP_ENDPOINT : A2LXCP_NODE
    {
        internal A2LXCP_ENDPOINT(int startLine) : base(startLine) 
        {
            // These are the values kept when the alignment token or the optional buffer-size
            // keyword does not change them.
            Alignment = XCP_ALIGNMENT._8_BIT;
            HostBufferSize = 65535;
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public byte EPNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_TRANSFER TransferType { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public UInt16 MaxPktSize { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte EPPollInterval { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public XCP_MESSAGE_PACKING Packing { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_ALIGNMENT._8_BIT)]
        public XCP_ALIGNMENT Alignment { get; set; }

        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [DefaultValue(typeof(UInt16), "0xFF")]
        public UInt16 HostBufferSize { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            // Math.Min caps values at 255 before the byte cast; for example, 400 becomes 255.
            EPNo = (byte)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)Byte.MaxValue);
            TransferType = this.parse2Enum<XCP_TRANSFER>(parameterList[paramIdx++], parser, false);
            MaxPktSize = (UInt16)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)UInt16.MaxValue);
            EPPollInterval = (byte)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)Byte.MaxValue);
            // Packing and alignment tokens carry fixed prefixes of 16 and 9 characters, which are
            // cut off before the enum lookup. A token shorter than its prefix makes Substring
            // throw.
            Packing = this.parse2Enum<XCP_MESSAGE_PACKING>(parameterList[paramIdx++].Substring(16), parser, false);
            Alignment = this.parse2Enum<XCP_ALIGNMENT>(parameterList[paramIdx++].Substring(9), parser, false);

            // Each entry is compared with the keyword constant, and a match consumes the next
            // token as the value, so the last occurrence wins. The final entry is never tested as
            // a keyword.
            while (paramIdx < parameterList.Count - 1)
                if (parameterList[paramIdx++] == A2LC_RECOMMENDED_HOST_BUFSIZE)
                    HostBufferSize = Math.Min((UInt16)parameterList[paramIdx++].parse2IntVal(), UInt16.MaxValue);
            return true;
        }
    }
}
